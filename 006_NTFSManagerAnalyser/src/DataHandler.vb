' Moves old scan-setting rows into new scan-settings tables in a Jet database, and holds the
' shared host, domain, tab and export state that callers set. The class is COM-visible through its
' ProgId, so late-bound clients can create it and reach the public fields and properties. The
' property block wraps those fields and returns fixed category name arrays. Two private upgrade
' routines each open their own ADODB connection to the database file. Each reads the old table in
' passes and inserts matching rows into the settings table, checking tblScheduleMain so that only
' rows whose task still exists keep a task name.
Imports NTFSManagerCommon.mGlob
Imports Data
<System.Runtime.InteropServices.ProgId("DataHandler_NET.DataHandler")>
Partial Public Class DataHandler

#Region "Declaration"
    Private Const DefaultTimeout As Short = 10
    Private IsSuspended As Boolean
    Private _exportMode As Integer
    Private StatusText As String
    ''' <summary>
    ''' GStrDomain and GStrHost are public and also back the GStr_Domain and GStr_Host properties,
    ''' so a value written through either route is seen through the other.
    ''' </summary>
    Public GStrDomain As String
    Public GStrHost As String
    Public GStr_Tab As String
    Public GStr_FileName As String
    Public ParentForm As Object
    Public Gstr_ExportFormat As String
    Public Gstr_ExportPath As String
    Public GStr_Interactive As String
    Public GGrid As Object
    Public IsComparison As Boolean
    Public Processing As Boolean
    Public GstrCustomDomainName As String
    Public Gstr_TableTimeStamp As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Enum Mode
    ''' </summary>
    Public Property EnumMode() As Integer
        Get
            EnumMode = _exportMode
        End Get
        Set(ByVal Value As Integer)
            ' Any integer is accepted; no range check is made on the mode.
            _exportMode = Value
        End Set
    End Property


    ''' <summary>
    ''' Host Name
    ''' </summary>
    Public Property GStr_Host() As String
        Get
            GStr_Host = GStrHost
        End Get
        Set(ByVal Value As String)
            GStrHost = Value
        End Set
    End Property

    ''' <summary>
    ''' Domain Name
    ''' </summary>
    Public Property GStr_Domain() As String
        Get
            GStr_Domain = GStrDomain
        End Get
        Set(ByVal Value As String)
            GStrDomain = Value
        End Set
    End Property

    ''' <summary>
    ''' Host Options
    ''' </summary>
    Public ReadOnly Property CompCategories() As String()
        Get
            ' Each call builds a new five-element array, so a caller that edits the returned array
            ' does not change later results.
            Dim categoryNames(4) As String
            categoryNames(0) = "Users"
            categoryNames(1) = "Policies"
            categoryNames(2) = "Services"
            categoryNames(3) = "SystemInfos"
            categoryNames(4) = "Resources"
            CompCategories = categoryNames
        End Get
    End Property

    ''' <summary>
    ''' Registry root keys
    ''' </summary>
    Public ReadOnly Property RegRootKeys() As String()
        Get
            Dim rootKeyNames(3) As String
            rootKeyNames(0) = "HKEY_LOCAL_MACHINE"
            rootKeyNames(1) = "HKEY_USERS"
            rootKeyNames(2) = "HKEY_CLASSES_ROOT"
            rootKeyNames(3) = "HKEY_CURRENT_USER"
            RegRootKeys = rootKeyNames
        End Get
    End Property

    ''' <summary>
    ''' Application Path
    ''' </summary>
    Public Property GStr_Path() As String
        Get
            ' Unlike GStr_Host and GStr_Domain, this wraps GStr_AppPath rather than one of the
            ' fields declared above.
            GStr_Path = GStr_AppPath
        End Get
        Set(ByVal Value As String)
            GStr_AppPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Resource Name
    ''' </summary>
    Public Property GStr_Resource() As String
        Get
            GStr_Resource = GStr_ResourceName
        End Get
        Set(ByVal Value As String)
            GStr_ResourceName = Value
        End Set
    End Property

    ''' <summary>
    ''' Export Options
    ''' </summary>
    Default Public ReadOnly Property ExportPlusCategories(ByVal blnForDomain As Boolean) As String()
        Get
            ' As the default property, it can be read as handler(True) for {"Domains"} or
            ' handler(False) for {"Shares and Resources"}; each result holds exactly one element.
            Dim arrStr() As String
            If blnForDomain = True Then
                ReDim arrStr(0)
                arrStr(0) = "Domains"
            Else
                ReDim arrStr(0)
                arrStr(0) = "Shares and Resources"
            End If
            ExportPlusCategories = arrStr
        End Get
    End Property

    ''' <summary>
    ''' Display name of the current tab
    ''' </summary>
    Public ReadOnly Property DisplayTab() As Object
        Get
            On Error GoTo ErrorHandler
            Dim str_Tab, str_Category, str_ResourceType As String
            ' Only the text before the first dash is taken as the category; later dashes stay in
            ' the resource part. For "SystemInfos-Hardware" the dash is at position 12, so the
            ' category is "SystemInfos" and the result is "System Info-Hardware". "Users-Local"
            ' and a tab name with no dash are returned unchanged.
            If InStr(GStr_Tab, "-") > 0 Then
                str_Category = Mid(GStr_Tab, 1, InStr(GStr_Tab, "-") - 1)
                str_ResourceType = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
                If str_Category = "SystemInfos" Then
                    str_Tab = "System Info" & "-" & str_ResourceType
                Else
                    str_Tab = GStr_Tab
                End If
            Else
                str_Tab = GStr_Tab
            End If
            DisplayTab = str_Tab
            Exit Property
ErrorHandler:
            ' After logging, the property returns Nothing because DisplayTab was never assigned.
            WriteToLog(Err.Number, Err.Description, "DataHandler", "DisplayTab")
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    '''Upgrade domain settings
    ''' </summary>
    Private Sub MoveDomainScanSettingsToNewTable(ByRef GStrDataPath As String, ByRef strTableName As String, ByRef strScanSettingsTable As String)
        ' With Resume Next in the handler, a failing statement is logged and skipped. A bad insert
        ' costs only that row, and the loops go on.
        On Error GoTo ErrorHandler
        Dim VBlnHasData As Boolean
        Dim VSrtSQL As String
        Dim VObjConn As Object
        Dim VrdoRecordSet_ As Object
        Dim VlngOptionNumber As Short
        Dim HasDefault As Boolean
        Dim VStrCmd As String

        ' The column list is left open on purpose: each insert appends either ") Values(" or ",
        ' [TaskName]) Values(", so one prefix serves both the form with a task name and the form
        ' without.
        VSrtSQL = "Insert into " & strScanSettingsTable & "([Domain Name], [Scan Option], [Report Name]"

        VObjConn = CreateObject("ADODB.Connection")
        ' Late-bound ADO through the Jet 4.0 OLE DB provider, with GStrDataPath used as the
        ' database file.
        VObjConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & GStrDataPath)

        ' If Open failed, the handler resumes here with State 0 (closed), and the whole migration
        ' is skipped.
        If VObjConn.State Then

            VrdoRecordSet_ = CreateObject("ADODB.Recordset")
            ' CursorLocation 3 is a client-side cursor. Each Open below uses cursor type 0
            ' (forward-only) and lock type 1 (read-only), since rows are only read once in order.
            VrdoRecordSet_.CursorLocation = 3
            'Upgrade default scan option settings
            VlngOptionNumber = 0
            VrdoRecordSet_.Open("Select [TaskName], [Domain Name], [Option Number] from " & strTableName & " Where [TaskName] = " & DatabaseModule.Quotes("summary") & " And [Option Number] = " & VlngOptionNumber, VObjConn, 0, 1)
            ' A source that could not be opened leaves the recordset closed (State 0), and its loop is skipped.
            While VrdoRecordSet_.State AndAlso Not VrdoRecordSet_.EOF
                ' For domain CORP this becomes "Insert into <settings table>([Domain Name], [Scan
                ' Option], [Report Name]) Values(<quoted CORP>, 0, <quoted Domains-Summary>)",
                ' with no task name, as the default option.
                VStrCmd = VSrtSQL & ") Values(" & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value) & ", " & VlngOptionNumber & ", " & DatabaseModule.Quotes("Domains-Summary") & ")"
                VObjConn.execute(VStrCmd, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                VrdoRecordSet_.MoveNext()
            End While
            VrdoRecordSet_.Close()
            ' Computed once before the custom pass: it records whether a "summary" task of type
            ' "Standard" exists, which decides whether custom rows keep their task name.
            HasDefault = DatabaseModule.HasData("Select [TaskName] from tblScheduleMain where [TaskName] = " & DatabaseModule.Quotes("summary") & " And [TaskType] = " & DatabaseModule.Quotes("Standard"), GStrDataPath)
            'Upgrade custom scan option settings 
            VlngOptionNumber = 1
            VrdoRecordSet_.Open("Select [TaskName], [Domain Name], [Option Number] from " & strTableName & " Where [TaskName] = " & DatabaseModule.Quotes("summary") & " And [Option Number] = " & VlngOptionNumber, VObjConn, 0, 1)
            While VrdoRecordSet_.State AndAlso Not VrdoRecordSet_.EOF
                VBlnHasData = DatabaseModule.HasData("Select [TaskName] from tblDomSummaryHostsList  where [TaskName] = " & DatabaseModule.Quotes("summary") & " and [Domain Name] = " & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value), GStrDataPath)
                ' Reset on each row so that a row taking no branch below does not run the previous
                ' row's command again.
                VStrCmd = vbNullString
                ' There are three cases. With a host list and a standard summary task, the insert
                ' includes the task name. With a host list but no standard task, nothing is
                ' inserted. Without a host list, the insert has no task name.
                If VBlnHasData = True Then
                    If HasDefault Then
                        VStrCmd = VSrtSQL & ", [TaskName]) Values(" & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value) & ", " & VlngOptionNumber & ", " & DatabaseModule.Quotes("Domains-Summary") & ", " & DatabaseModule.Quotes(VrdoRecordSet_("TaskName").Value) & ")"
                    End If
                Else
                    VStrCmd = VSrtSQL & ") Values(" & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value) & ", " & VlngOptionNumber & ", " & DatabaseModule.Quotes("Domains-Summary") & ")"
                End If
                If Len(VStrCmd) > 0 Then VObjConn.execute(VStrCmd, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                VrdoRecordSet_.MoveNext()
            End While
            VrdoRecordSet_.Close()

            'Export plus domain settings upgrade
            'store the current settings and new table data for ----tbldomSummary----
            VrdoRecordSet_.Open("Select [TaskName], [Domain Name], [Option Number] from " & strTableName & " Where [TaskName] <> " & DatabaseModule.Quotes("summary"), VObjConn, 0, 1)
            While VrdoRecordSet_.State AndAlso Not VrdoRecordSet_.EOF
                VBlnHasData = DatabaseModule.HasData("Select [TaskName] from tblScheduleMain where [TaskName] = " & DatabaseModule.Quotes(VrdoRecordSet_("TaskName").Value), GStrDataPath)
                If VBlnHasData Then
                    ' Here the option number is passed through Quotes, while the two summary
                    ' passes write it as a bare numeric literal.
                    VStrCmd = VSrtSQL & ", [TaskName]) Values(" & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value) & ", " & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Option Number").Value) & ", " & DatabaseModule.Quotes("Domains-Summary") & ", " & DatabaseModule.Quotes(VrdoRecordSet_("TaskName").Value) & ")"
                    VObjConn.execute(VStrCmd, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                End If
                VrdoRecordSet_.MoveNext()
            End While
            VObjConn.Close()
        End If
        VrdoRecordSet_ = Nothing
        VObjConn = Nothing
        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "Datahandler", "MoveDomainScanSettingsToNewTable")
        Resume Next
    End Sub

    ''' <summary>
    '''Upgrade host settings
    ''' </summary>
    Private Sub MigrateHostScanSettings(ByRef GStrDataPath As String, ByRef strTableName As String, ByRef strScanSettingsTable As String)
        ' There is no error handler here, so a failed open, query or insert raises to the caller
        ' and the remaining rows are not migrated.
        Dim VBlnHasData As Boolean
        Dim VSrtSQL, VStrCmd As String
        Dim VObjConn As Object
        Dim VrdoRecordSet_ As Object

        VObjConn = CreateObject("ADODB.Connection")
        VObjConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & GStrDataPath)

        If VObjConn.State Then
            VrdoRecordSet_ = CreateObject("ADODB.Recordset")
            VSrtSQL = "Insert into " & strScanSettingsTable & "([Domain Name], [Host Name], [Report Name]"
            ' The first pass copies rows with no task name as plain domain and host entries under
            ' the "Domains-Summary" report.
            VrdoRecordSet_.Open("Select [TaskName], [Domain Name], [Host Name] from " & strTableName & " where [TaskName] is null", VObjConn, 0, 1)
            If VrdoRecordSet_.State Then
                While Not VrdoRecordSet_.EOF

                    VStrCmd = VSrtSQL & ") Values(" & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value) & ", " & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Host Name").Value) & ", " & DatabaseModule.Quotes("Domains-Summary") & ")"
                    VObjConn.execute(VStrCmd, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                    VrdoRecordSet_.MoveNext()
                End While
                VrdoRecordSet_.Close()
            End If

            'store the current settings and new table data for ----summary Hosts Taskname----
            VrdoRecordSet_.Open("Select [TaskName], [Domain Name], [Host Name] from " & strTableName & " where [TaskName] is not null order by [TaskName]", VObjConn, 0, 1)

            If VrdoRecordSet_.State Then
                ' The task-name column is appended once, before the loop. Appending it inside the
                ' loop would repeat it in the column list on every row.
                VSrtSQL = VSrtSQL & ", [TaskName]"
                While Not VrdoRecordSet_.EOF
                    ' Rows whose task no longer exists in tblScheduleMain are dropped instead of
                    ' being copied.
                    VBlnHasData = DatabaseModule.HasData("Select [TaskName] from tblScheduleMain where [TaskName] = " & DatabaseModule.Quotes(VrdoRecordSet_("TaskName").Value), GStrDataPath)
                    If VBlnHasData Then
                        VStrCmd = VSrtSQL & ") Values(" & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Domain Name").Value) & ", " & DatabaseModule.Quotes(VrdoRecordSet_.Fields("Host Name").Value) & ", " & DatabaseModule.Quotes("Domains-Summary") & ", " & DatabaseModule.Quotes(VrdoRecordSet_("TaskName").Value) & ")"
                        VObjConn.execute(VStrCmd, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                    End If
                    VrdoRecordSet_.MoveNext()

                End While
                VrdoRecordSet_.Close()
            End If
            VObjConn.Close()
        End If
        VrdoRecordSet_ = Nothing
        VObjConn = Nothing
    End Sub
#End Region

End Class
