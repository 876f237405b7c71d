' Declares shared enums and interop structures, and holds four routines for permission-change
' reports. Two routines take a DataTable of results and build a header list: report name,
' generation date, domain or server, view mode and date range. They then hand the table either to
' a report viewer manager for display or export, or to a Mailer for e-mail. The other two work on
' the tblViewReport table: ModifierReport appends one modify-permission row and LoadReportView
' reads the whole table into a DataGridView. Both database routines branch on
' NTFSManagerCommon.ADConnectionManager.BackEndDatabase to choose between the ADODB helpers and
' the Ex helpers, and each opens and closes its own connection.
Imports Pelvera.DirectoryServices

Namespace ReportScheduling
Partial Friend Module DomainTreeHelpers

    Public Delegate Sub ReportCallback()

    ''' <summary>
    ''' Values 0 and 1; LoadReportView compares BackEndDatabase against these members.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication
        SQLAuthentication
    End Enum

    ''' <summary>
    ''' Explicit values 0 (all accounts) and 1 (selected accounts only).
    ''' </summary>
    Public Enum AccountRemoveMode
        RemoveallAccount = 0
        RemoveselectedAccount = 1
    End Enum

    ''' <summary>
    ''' Passed ByRef to SHAppBarMessage, so the field order and Int32 widths must stay as they are,
    ''' with Rect embedded inline; a VB Structure keeps sequential layout by default.
    ''' </summary>
    Public Structure AppBarData
        Public cbSize As Int32
        Public hwnd As Int32
        Public uCallbackMessage As Int32
        Public uEdge As Int32
        Public Bounds As Rect
        Public lParam As Int32
    End Structure

    ''' <summary>
    ''' Four Int32 edges in left, top, right, bottom order, embedded in AppBarData as Bounds;
    ''' reordering them would shift what the native call writes into each field.
    ''' </summary>
    Public Structure Rect
        Public Left_Renamed As Int32
        Public Top As Int32
        Public Right_Renamed As Int32
        Public Bottom As Int32
    End Structure

    ' The shell's taskbar query (a Windows host call) that GetTaskBarHeight makes with AppBarData.
    Private Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As AppBarData) As Integer

    ''' <summary>
    ''' Bit flags of the directory userAccountControl attribute; each member is a distinct power of
    ''' two, so they combine with Or and test with And. For example NORMAL_ACCOUNT 512 Or
    ''' ACCOUNTDISABLE 2 gives 514, and 514 And 2 is non-zero, marking the account disabled.
    ''' </summary>
    Public Enum UserAccountFlags
        ADS_UF_SCRIPT = 1
        ADS_UF_ACCOUNTDISABLE = 2
        ADS_UF_HOMEDIR_REQUIRED = 8
        ADS_UF_LOCKOUT = 16
        ADS_UF_PASSWD_NOTREQD = 32
        ADS_UF_PASSWD_CANT_CHANGE = 64
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = 128
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = 256
        ADS_UF_NORMAL_ACCOUNT = 512
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = 2048
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = 4096
        ADS_UF_SERVER_TRUST_ACCOUNT = 8192
        ADS_UF_DONT_EXPIRE_PASSWD = 65536
        ADS_UF_MNS_LOGON_ACCOUNT = 131072
        ADS_UF_SMARTCARD_REQUIRED = 262144
        ADS_UF_TRUSTED_FOR_DELEGATION = 524288
        ADS_UF_NOT_DELEGATED = 1048576
        ADS_UF_USE_DES_KEY_ONLY = 2097152
        ADS_UF_DONT_REQUIRE_PREAUTH = 4194304
        ADS_UF_PASSWORD_EXPIRED = 8388608
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = 16777216
        ADS_UF_PARTIAL_SECRETS_ACCOUNT = 67108864
    End Enum

    ''' <summary>
    ''' Eight sequential Int32 fields, with pointer-like members such as pIDLRoot and lpfnCallback
    ''' held as 32-bit integers; the field order is the layout any native receiver sees.
    ''' </summary>
    Public Structure BrowseInfo
        Public hWndOwner As Int32
        Public pIDLRoot As Int32
        Public pszDisplayName As Int32
        Public lpszTitle As Int32
        Public ulFlags As Int32
        Public lpfnCallback As Int32
        Public lParam As Int32
        Public iImage As Int32
    End Structure

    ''' <summary>
    ''' MDB is 0 and SQL is 1; ModifierReport compares BackEndDatabase with MDB, which shares the
    ''' value 0 with AuthenticationMode.WindowsAuthentication.
    ''' </summary>
    Public Enum DatabaseType
        MDB
        SQL
    End Enum

    ''' <summary>
    ''' Implicit values 0 to 3, in the same order as ADO's cursor type constants, so members can be
    ''' passed straight to the recordset open calls.
    ''' </summary>
    Public Enum CursorType
        adOpenForwardOnly
        adOpenKeyset
        adOpenDynamic
        adOpenStatic
    End Enum

    ''' <summary>
    ''' Starts at 1, so the following members become 2, 3 and 4, matching ADO's lock type numbering.
    ''' LoadReportView uses read-only (1) and ModifierReport's insert uses optimistic (3).
    ''' </summary>
    Public Enum LockType
        adLockReadOnly = 1
        adLockPessimistic
        adLockOptimistic
        adLockBatchOptimistic
    End Enum

    ''' <summary>
    ''' TaskTypeUnknown is -1, so the implicit members after it take 0 and 1.
    ''' </summary>
    Public Enum TaskType2
        TaskTypeUnknown = -1
        TaskTypeStandard
        TaskTypeBuiltin
    End Enum

    ''' <summary>
    ''' Explicit 2 and 3 follow ADO's cursor location numbering; there is no member for 1.
    ''' </summary>
    Public Enum CursorLocation As Integer
        adUseServer = 2
        adUseClient = 3
    End Enum


    ''' <summary>
    ''' Builds a report from ResultTable and, depending on the show type, either shows it in a
    ''' viewer window or loads it and opens the export dialog. ObjFrm is late-bound and must expose
    ''' ReportHeaderName and Handle. Returns True only when the table has rows, the report was
    ''' created, and loading succeeded (plus the export dialog on the non-window path). An empty
    ''' table returns False without creating a viewer.
    ''' </summary>
    Public Function ShowReportViewerForPermissionChangeReports(ByVal ObjFrm As Object, _
                                                                                            ByVal ResultTable As DataTable, _
                                                                                            ByVal FromDate As Date, _
                                                                                            ByVal ToDate As Date, _
                                                                                            ByVal SelectionMode As String, _
                                                                                            ByVal iReportViewerShowType As NTFSManagerCommon.ReportViewerShowTypeEnum, _
                                                                                            Optional ByVal FieldDisplayName As String = "", _
                                                                                            Optional ByVal strDomainName As String = "Nothing", _
                                                                                            Optional ByVal strHostName As String = "Nothing", _
                                                                                            Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean

        Dim mReportViewer As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim Result As Boolean
        Dim EvalMode As Boolean
        Dim IsResultExists As Boolean = False
        Dim ReportHeaderName As String = ""
        ' Holds 0 or -1; the Finally block turns it into the return value through CBool, so -1
        ' gives True and 0 gives False.
        Dim sngToDisplay As Short = 0


        Try
            ' Evaluation licensing flag, passed on to the viewer constructor.
            If NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval Then
                EvalMode = True
            Else
                EvalMode = False
            End If
            ReportHeaderName = ObjFrm.ReportHeaderName
            Cursor.Current = Cursors.WaitCursor
            ' Freezes redraw of the form while the report is built; the Finally block releases it
            ' with LockWindowUpdate(0) on every exit path, errors included.
            Call LockWindowUpdate(ObjFrm.Handle.ToInt32)
            IsResultExists = IIf(ResultTable.Rows.Count > 0, True, False)
            If IsResultExists = True Then
                Err.Clear()
                ' The two constructions differ only in the ninth and tenth Boolean arguments,
                ' chosen by whether the report goes to a window or to export.
                If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                    mReportViewer = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", "2.2", "NTFS Security Manager", NTFSManagerCommon.mGlob.CurrentPath(, False), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), EvalMode, NTFSManagerCommon.mGlob.gstrLicenseDisplayName, 10, True, False, True, False)
                Else
                    mReportViewer = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", "2.2", "NTFS Security Manager", NTFSManagerCommon.mGlob.CurrentPath(, False), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), EvalMode, NTFSManagerCommon.mGlob.gstrLicenseDisplayName, 10, False, True, True, False)
                End If

                ' Replaces ':' '/' and '=' with '-'; for example 'Changes: C:/Data' becomes
                ' 'Changes- C--Data'.
                ReportHeaderName = ReportHeaderName.Replace(":", "-")
                ReportHeaderName = ReportHeaderName.Replace("/", "-")
                ReportHeaderName = ReportHeaderName.Replace("=", "-")
                mReportViewer.AddReportHeader("Report Name", ReportHeaderName)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    mReportViewer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If

                ' Both optional names default to the text 'Nothing', so the location header is
                ' skipped only when both still hold it. Otherwise a non-empty domain is used, and
                ' the host is used only when the domain is the empty string.
                If Not (strDomainName = "Nothing" And strHostName = "Nothing") Then
                    If Not (strDomainName = "") Then
                        mReportViewer.AddReportHeader("Domain ", strDomainName)
                    Else
                        mReportViewer.AddReportHeader("Server ", strHostName)
                    End If
                End If
                If Not String.IsNullOrEmpty(SelectionMode) Then
                    mReportViewer.AddReportHeader("View Mode", SelectionMode)
                End If
                ' FromDate and ToDate are Date values whose string conversions are never empty, so
                ' both date headers are added on every call that reaches here.
                If Not String.IsNullOrEmpty(FromDate) And Not String.IsNullOrEmpty(ToDate) Then
                    With mReportViewer
                        .AddReportHeader("From", FromDate)
                        .AddReportHeader("To", ToDate)
                    End With
                End If

                ' The report is generated from the table before any display; if creation fails the
                ' method returns False without loading a viewer.
                Result = mReportViewer.CreateReportUsingDataTable(ResultTable)
                If Result Then
                    If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                        If mReportViewer.LoadReportViewer Then
                            sngToDisplay = -1
                        End If
                    Else
                        ' In export mode the viewer is loaded first, and the call counts as
                        ' success only if the export dialog also reports True.
                        If mReportViewer.LoadReportViewer Then
                            If mReportViewer.ShowExportDialog Then
                                sngToDisplay = -1
                            End If
                        End If
                    End If

                End If
            End If
        Catch
            ' Errors are logged through the VB Err object under this routine's label, and the
            ' result is forced to False.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowReportViewerForPermissionReports")
            sngToDisplay = 0
        Finally
            Call LockWindowUpdate(0)
            mReportViewer = Nothing
            ShowReportViewerForPermissionChangeReports = CBool(sngToDisplay)
        End Try
    End Function
    ''' <summary>
    ''' Opens an e-mail dialog that sends DtResultTable as a report, using the same header rules as
    ''' the viewer routine plus file-name cleanup of the caption. Returns True only when the mailer
    ''' reports Success; a status of OK still saves SMTP settings but returns False.
    ''' </summary>
    Public Function EmailReportViewerDataEXForPermissionChangeData(ByVal ObjFrm As Object, ByVal DtResultTable As DataTable, _
                                                         ByVal FromDate As Date, ByVal ToDate As Date, _
                                                         ByVal SelectionMode As String, _
                                                         Optional ByVal FieldDisplayName As String = "", _
                                                         Optional ByVal strDomainName As String = "Nothing", _
                                                         Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim IsConnected As Boolean

        Dim objMailer As Mailer = Nothing
        Dim EvalMode As Boolean
        Dim sngToDisplay As Short
        Dim intMailStatus As Integer
        Dim strReportcaption As String = ""
        Dim strXMLFileName As String = String.Empty
        Dim GSmtpserverSettings As String = String.Empty

        IsConnected = False

        sngToDisplay = 0

        Dim dsResults As DataSet = Nothing

        Try

            If NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval Then
                EvalMode = True
            Else
                EvalMode = False
            End If

            'For Title of Email
            strReportcaption = ObjFrm.ReportHeaderName


            Cursor.Current = Cursors.WaitCursor
            Call LockWindowUpdate(ObjFrm.Handle.ToInt32)
            ' Registry reports cap the caption: at 50 or more characters it is cut to the first
            ' 48, so a 60-character name keeps characters 0 to 47, and the cut is logged.
            If isregistryreport = True Then
                If strReportcaption.Length >= 50 Then
                    NTFSManagerCommon.mGlob.WriteToLog(0, "Report name is longer than 50 characters and has been truncated", "NTFSMANAGER-Main-mGlob", "cmdSend_Click")
                    strReportcaption = strReportcaption.Substring(0, 50 - 2)

                End If

            End If
            ' For example, "A/B:C" becomes "A_B_C".
            If strReportcaption.Contains("/") Or strReportcaption.Contains("\") Or strReportcaption.Contains("|") Or strReportcaption.Contains("<") Or strReportcaption.Contains(">") Or strReportcaption.Contains("*") Or strReportcaption.Contains("?") Or strReportcaption.Contains(":") Or strReportcaption.Contains("""") Then
                ' Each of the nine characters not allowed in Windows file names becomes '_'; the
                ' surrounding If only skips the Replace calls when none of them occur.
                strReportcaption = strReportcaption.Replace("/", "_")
                strReportcaption = strReportcaption.Replace("\", "_")
                strReportcaption = strReportcaption.Replace("|", "_")
                strReportcaption = strReportcaption.Replace("<", "_")
                strReportcaption = strReportcaption.Replace(">", "_")
                strReportcaption = strReportcaption.Replace("*", "_")
                strReportcaption = strReportcaption.Replace("?", "_")
                strReportcaption = strReportcaption.Replace(":", "_")
                strReportcaption = strReportcaption.Replace("""", "_")

            End If
            ' strXMLFileName and GSmtpserverSettings start empty and are passed to
            ' GetPreviousSettings before being given to the Mailer constructor as its last two
            ' arguments.
            Call GetPreviousSettings(strXMLFileName, GSmtpserverSettings)
            objMailer = New Mailer("NTFS Security Manager", NTFS_AUDITOR, "2.2", strReportcaption, NTFSManagerCommon.mGlob.CurrentPath(, True), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), EvalMode, 10, strXMLFileName, GSmtpserverSettings)

            IsConnected = True
            If IsConnected Then
                ' By now ':' and '/' have already been turned into '_', so only '=' changes here;
                ' for example 'A=B/C' became 'A=B_C' above and now becomes 'A-B_C'.
                strReportcaption = strReportcaption.Replace(":", "-")
                strReportcaption = strReportcaption.Replace("/", "-")
                strReportcaption = strReportcaption.Replace("=", "-")
                objMailer.AddReportHeader("Report Name", strReportcaption)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    objMailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' Unlike the viewer routine, this also requires one name to be non-empty. When
                ' both names keep their 'Nothing' default, the inner test fails and no location
                ' header is added. The host is used only when the domain is the empty string.
                If Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName) Then
                    If Not (strDomainName = "Nothing") Or Not (strHostName = "Nothing") Then
                        If Not (strDomainName = "") Then
                            objMailer.AddReportHeader("Domain ", strDomainName)
                        Else
                            objMailer.AddReportHeader("Server ", strHostName)
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(SelectionMode) Then
                    objMailer.AddReportHeader("View Mode", SelectionMode)
                End If
                ' As in the viewer routine, the Date arguments always convert to non-empty text,
                ' so both date headers are added.
                If Not String.IsNullOrEmpty(FromDate) And Not String.IsNullOrEmpty(ToDate) Then
                    With objMailer
                        .AddReportHeader("From", FromDate)
                        .AddReportHeader("To", ToDate)
                    End With
                End If

            End If
            ' The dialog receives the table directly, and its integer result is compared with the
            ' library's EMailStaus values.
            intMailStatus = objMailer.ShowEmailDialog(DtResultTable)
            ' Both OK and Success persist the SMTP server and sender, but only when a sender
            ' address was entered.
            If intMailStatus = Pelvera.DirectoryServices.EMailStaus.OK Or intMailStatus = Pelvera.DirectoryServices.EMailStaus.Success Then
                If Not String.IsNullOrEmpty(objMailer.FromAddress) Then
                    Call StoreConfigSettings(objMailer.SMTPServerName, objMailer.FromAddress)
                End If
            End If
            ' -1 marks a sent mail and becomes True through CBool in the Finally block.
            If intMailStatus = Pelvera.DirectoryServices.EMailStaus.Success Then sngToDisplay = -1

        Catch
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "EmailReportViewerDataExForPermissionData")
            sngToDisplay = 0
        Finally
            Call LockWindowUpdate(0)

            objMailer = Nothing
            EmailReportViewerDataEXForPermissionChangeData = CBool(sngToDisplay)
            dsResults = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Fills the grid with every row of the tblViewReport table. On Error Resume Next lets each
    ''' failing step fall through to the next, so a failed open leaves the grid's previous data
    ''' source in place and raises nothing to the caller.
    ''' </summary>
    Public Sub LoadReportView(ByVal viewreport As DataGridView)
        On Error Resume Next
        Dim setting As String
        Dim Con As Object = Nothing
        Dim Rst As Object = Nothing
        Dim IsConnected As Boolean
        Dim IsRecordsetOpened As Boolean = False
        Dim achrTableResName As String = String.Empty
        IsConnected = False


        ' Windows authentication uses a late-bound ADODB connection to the database named by
        ' DbName. SQL authentication uses the Ex helpers with the single SQL database and also
        ' fetches a table-name prefix.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = AuthenticationMode.WindowsAuthentication Then
            Con = CreateObject("ADODB.Connection")
            IsConnected = OpenConnection(Con, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = AuthenticationMode.SQLAuthentication Then
            IsConnected = OpenDBConnectionEx(Con, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            achrTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("ViewReport")
        End If


        If IsConnected Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = AuthenticationMode.WindowsAuthentication Then
                Rst = CreateObject("ADODB.Recordset")
                setting = "Select * from [tblViewReport]"
                IsRecordsetOpened = OpenRecordSet(Rst, setting, Con, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = AuthenticationMode.SQLAuthentication Then
                ' The prefix is placed directly before the table name, so a prefix P queries
                ' [PtblViewReport].
                setting = "Select * from [" & achrTableResName & "tblViewReport]"
                IsRecordsetOpened = OpenRecordsetEx(Con, Rst, setting)
            End If


            If IsRecordsetOpened Then
                Dim dtView As New DataTable
                Dim daView As New System.Data.OleDb.OleDbDataAdapter
                ' OleDbDataAdapter.Fill accepts an ADO Recordset object and copies its rows into
                ' dtView, which then becomes the grid's data source.
                daView.Fill(dtView, Rst)
                viewreport.DataSource = dtView
                ' Closing follows the same backend choice as opening, with the recordset closed
                ' before the connection.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = AuthenticationMode.WindowsAuthentication Then
                    CloseRecordset(Rst, True)
                Else
                    CloseRecordsetEx(Rst)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = AuthenticationMode.WindowsAuthentication Then
                CloseConnection(Con)
            Else
                CloseDBConnectionEx(Con)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Appends one row describing a permission modification to the view report table, after first
    ''' calling the backend's zap routine on that table. Each call opens its own connection and
    ''' closes it before returning.
    ''' </summary>
    Public Sub ModifierReport(ByVal permissionsession As String, ByVal path As String, ByVal Accountname As String, ByVal Permissions As String, ByVal IsBasicPermissions As Boolean, ByVal AceType As String, ByVal Status As String, Optional ByVal Applyonto As String = "This folder, subfolders and files")
        Dim reportDate As String
        Dim IsConnected As Boolean
        Dim RstMain As Object = Nothing
        Dim ConMain As Object = Nothing
        Dim IsRecordsetOpen As Boolean
        IsConnected = False
        IsRecordsetOpen = False
        reportDate = Nothing
        Try
            ' Current local time as text in the current culture's format; that text contains no
            ' braces, so String.Format returns it unchanged.
            reportDate = String.Format(DateTime.Now)
            ' BackEndDatabase is compared with DatabaseType.MDB here. Its value 0 equals
            ' AuthenticationMode.WindowsAuthentication, so this takes the same branch as the ADODB
            ' path in LoadReportView.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                ' The zap runs before the connection is opened, so the row added below is not
                ' touched by it.
                Call Zap("tblViewReport", StartupHelpers.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                ConMain = CreateObject("ADODB.Connection")
                IsConnected = OpenConnection(ConMain, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
            Else
                ' The SQL side uses the fixed table name [ViewReporttblViewReport] rather than
                ' asking GetTableResName as LoadReportView does.
                Call ZapSQLTable("[ViewReporttblViewReport]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                IsConnected = OpenDBConnectionEx(ConMain, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If

            If IsConnected Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    RstMain = CreateObject("ADODB.Recordset")
                    ' The 1=2 filter matches no rows, so the recordset opens empty but still
                    ' carries the table's columns, which is all AddNew needs; optimistic locking
                    ' allows the later Update.
                    IsRecordsetOpen = OpenRecordSet(RstMain, "Select * from [tblViewReport] where 1=2", ConMain, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    IsRecordsetOpen = OpenRecordsetEx(ConMain, RstMain, "Select * from [ViewReporttblViewReport] where 1=2")
                End If
                If IsRecordsetOpen Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Columns are addressed by name strings, some with spaces, so they must
                        ' match the table exactly. TaskName is always the fixed text '<Modify
                        ' permissions>', and Action Performed takes permissionsession.
                        RstMain.AddNew()
                        RstMain("TaskName") = "<Modify permissions>"
                        RstMain("Share Path") = path
                        RstMain("Account Name") = Accountname
                        RstMain("Permissions") = Permissions
                        RstMain("ApplyOnTo") = Applyonto
                        RstMain("AccessType") = AceType
                        RstMain("Action Performed") = permissionsession
                        RstMain("Date") = reportDate
                        RstMain("Task Status") = Status

                        ' Update commits the row built since AddNew.
                        RstMain.Update()
                    End If

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(RstMain, True)
                    Else
                        CloseRecordsetEx(RstMain)
                    End If


                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(ConMain)
                Else
                    CloseDBConnectionEx(ConMain)
                End If
            End If
        Catch ex As Exception
            ' An exception skips the normal close steps, so CloseReportDbObjects releases whatever
            ' connection and recordset were left open.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ModifierReport")
            CloseReportDbObjects(ConMain, RstMain)
        End Try

    End Sub
End Module
End Namespace
