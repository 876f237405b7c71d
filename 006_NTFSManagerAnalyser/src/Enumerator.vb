' Runs share and user/group enumeration for a set of servers and records the results in an Access
' (MDB) or SQL backend, chosen on every step by ADConnectionManager.BackEndDatabase. Each Collect
' method follows the same order. When forced, it first deletes a server's earlier rows. It then
' skips servers that already have a status row for the report, hands the remaining servers to a
' late-bound ARKInfo COM object (or to ADObjectEnumeration for domain accounts), and finally reads
' back the report status. Every method reads N_Data_Handler, so GObj_DataHandler must be set
' before any Collect call; ConnectionMGRObject and the window handle are only passed on to
' ADObjectEnumeration.
Option Explicit On

Imports NTFSManagerDataCom
Imports NTFSManagerCommon
Imports Data

''' <summary>
''' The ProgId attribute gives COM clients the name Enumerator_NET.Enumerator, under which they can
''' create this class late-bound.
''' </summary>
<System.Runtime.InteropServices.ProgId("Enumerator_NET.Enumerator")> Public Class Enumerator

    ''' <summary>
    ''' Passed to DbName and SingleSQLDbName so the data handler can return the database this
    ''' component writes to.
    ''' </summary>
    Private Const Me_Name As String = "Enumerator"
    ''' <summary>
    ''' The next two names are compared with GStr_Tab after its "Reports-" prefix is removed, to
    ''' pick the data table.
    ''' </summary>
    Private Const MSysComputersTables As String = "Enumeration-Shares"
    Private Const MSysAccountsTables As String = "Enumeration-UserGroups"
    ''' <summary>
    ''' Used as the ReportName for domain controller accounts, in place of the data handler's
    ''' CollectionKey.
    ''' </summary>
    Private Const MSysDCAccountsTables As String = "Enumeration-UserGroupsDC"

    ''' <summary>
    ''' Supplies the tab name, collection key, application path, interactive flag and database
    ''' names; it stays Nothing until GObj_DataHandler is assigned.
    ''' </summary>
    Private N_Data_Handler As DataHandler
    Private l_ConnectionMGRObject As Object
    Private ll_PermissionsReportFolderNameWindowHandle As Int32

    Public Property PermissionsReportFolderNameWindowHandle() As Int32
        Get
            PermissionsReportFolderNameWindowHandle = ll_PermissionsReportFolderNameWindowHandle
        End Get
        Set(ByVal value As Int32)
            ll_PermissionsReportFolderNameWindowHandle = value
        End Set
    End Property

    ''' <summary>
    ''' Stored only so CollectUsersAndGroups can hand it to ADObjectEnumeration.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal value As Object)
            l_ConnectionMGRObject = value
        End Set
    End Property

    ''' <summary>
    ''' With Option Strict off, the Object value is converted to DataHandler at run time, so
    ''' assigning an object of another type raises InvalidCastException here.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal value As Object)
            N_Data_Handler = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read, and the loops below read it once per pass, so a change to GStr_Tab
    ''' between reads changes the table that is cleared.
    ''' </summary>
    Private ReadOnly Property GStr_TableNames() As String()
        Get
            Dim varTempArray() As String = Nothing
            ' Example: a GStr_Tab of "Reports-Enumeration-Shares" becomes "Enumeration-Shares",
            ' which matches MSysComputersTables and yields "[EnumerationtblShares]" on SQL or
            ' "[tblShares]" otherwise.
            Select Case Replace(N_Data_Handler.GStr_Tab, "Reports-", "")
                Case MSysAccountsTables
                    ReDim varTempArray(0)
                    ' SQL table names carry the "Enumeration" prefix and Access names do not; the
                    ' rest of the file follows the same pattern.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        varTempArray(0) = "[EnumerationtblAllAccounts]"
                    Else
                        varTempArray(0) = "[tblAllAccounts]"
                    End If
                Case MSysComputersTables
                    ReDim varTempArray(0)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        varTempArray(0) = "[EnumerationtblShares]"
                    Else
                        varTempArray(0) = "[tblShares]"
                    End If
            End Select
            ' CopyArray hands the caller its own array rather than the local one.
            GStr_TableNames = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(varTempArray)
        End Get
    End Property


    ''' <summary>
    ''' The three arrays are index-aligned, so entry i of the user and password arrays belongs to
    ''' server i. The result is True whenever the SQL recordsets open, including when no server
    ''' needs enumerating.
    ''' </summary>
    Public Function Collect(ByRef varServers As Object, ByRef varServerUserNames As Object, ByRef varServersPasswords As Object, ByVal ABForced As Boolean) As Boolean

        Dim iCount As Short
        Dim sCount As Short
        Dim objARKInfo As Object
        Dim Impl_DBConnection As Object
        Dim Impl_RecordsetEnumeration As Object
        Dim Impl_StatusRecordsetEnumeration As Object
        Dim Impl_ErrorRecordsetEnumeration As Object
        Dim GStr_Status_Info As String
        Dim Prev_DBName As String
        Dim Prev_CountQuery As String
        Dim StrServers() As String = Nothing
        Dim Arr_ServerUserAccounts() As String = Nothing
        Dim Arr_ServerPasswords() As String = Nothing
        Dim ItemCount As Short
        Prev_CountQuery = String.Empty
        Prev_DBName = String.Empty
        Impl_DBConnection = Nothing
        Impl_RecordsetEnumeration = Nothing
        Impl_StatusRecordsetEnumeration = Nothing
        Impl_ErrorRecordsetEnumeration = Nothing
        GStr_Status_Info = String.Empty
        With N_Data_Handler

            ' The return value starts as True and is set to False only when a SQL recordset fails
            ' to open.
            Collect = True
            ' -1 stands for an empty pending list; each server still needing enumeration raises it
            ' by one and becomes the new last index.
            ItemCount = -1

            ''For tblstatus table after forced scan
            ''if forced scan makes tblstatus of it servername empty
            If ABForced = True Then
                For iCount = 0 To UBound(varServers)
                    For sCount = 0 To UBound(GStr_TableNames)
                        ' Any backend other than MDB takes the ZapSQLTable branch against
                        ' SingleSQLDbName; only Access uses DeleteTableRows against DbName.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DeleteTableRows(GStr_TableNames(sCount), .DbName(Me_Name), "[ServerName]=" & DatabaseModule.Quotes("\\" & varServers(iCount)))
                        Else
                            DatabaseModule.ZapSQLTable(GStr_TableNames(sCount), .SingleSQLDbName(Me_Name), "[ServerName]=" & DatabaseModule.Quotes("\\" & varServers(iCount)))
                        End If
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DeleteTableRows("tblStatus", .DbName(Me_Name), "Src=" & DatabaseModule.Quotes("\\" & varServers(iCount)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                    Else
                        DatabaseModule.ZapSQLTable("[EnumerationtblStatus]", .SingleSQLDbName(Me_Name), "Src=" & DatabaseModule.Quotes("\\" & varServers(iCount)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                    End If
                Next
            End If
            ' A server that already has a status row is left out. Example: for servers {A, B, C}
            ' where only B has a row, ItemCount goes -1 to 0 to 1 and StrServers becomes {A, C}.
            For iCount = 0 To UBound(varServers)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Prev_CountQuery = "Select [ReportStatus] from tblstatus where [Src] = " & DatabaseModule.Quotes("\\" & varServers(iCount)) & " And [ReportName] = " & DatabaseModule.Quotes(.CollectionKey)
                    ' Prev_DBName keeps the value from the last pass and is later passed to
                    ' GetReportStatusWithTableName.
                    Prev_DBName = .DbName(Me_Name)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    Prev_CountQuery = "Select [ReportStatus] from [Enumerationtblstatus] where [Src] = " & DatabaseModule.Quotes("\\" & varServers(iCount)) & " And [ReportName] = " & DatabaseModule.Quotes(.CollectionKey)
                    Prev_DBName = .SingleSQLDbName(Me_Name)
                End If
                If DatabaseModule.HasData(Prev_CountQuery, Prev_DBName) = False Then
                    ItemCount = ItemCount + 1
                    ' All three arrays are grown together with Preserve, so each credential stays
                    ' at the same index as its server.
                    ReDim Preserve StrServers(ItemCount)
                    ReDim Preserve Arr_ServerUserAccounts(ItemCount)
                    ReDim Preserve Arr_ServerPasswords(ItemCount)
                    StrServers(ItemCount) = varServers(iCount)
                    Arr_ServerUserAccounts(ItemCount) = varServerUserNames(iCount)
                    Arr_ServerPasswords(ItemCount) = varServersPasswords(iCount)
                End If
            Next

            ' Nothing is pending, so the function returns True without creating the COM object or
            ' opening recordsets.
            If ItemCount = -1 Then
                Exit Function
            End If

            ' variables for DB & FS enumeration
            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
            With objARKInfo
                .bstrInteractive = N_Data_Handler.GStr_Interactive
                ' The error log file sits in the data handler's application path.
                .ErrorLogFileName = N_Data_Handler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' "where 1=2" matches no rows, so each recordset opens empty but still carries
                    ' the table's columns. ARKInfo receives them through rsSQLConnct, rsStatus and
                    ' rsErrorInfo. If any open fails, whatever was opened is closed, Collect is
                    ' set to False and the function exits early.
                    If GetSQLRecordSet(Impl_DBConnection, Impl_RecordsetEnumeration, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from " & GStr_TableNames(0) & " where 1=2") = False _
                        OrElse GetSQLRecordSet(Impl_DBConnection, Impl_StatusRecordsetEnumeration, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from [EnumerationtblStatus] where 1=2") = False _
                        OrElse GetSQLRecordSet(Impl_DBConnection, Impl_ErrorRecordsetEnumeration, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from [EnumerationtblError] where 1=2") = False Then
                        If Impl_RecordsetEnumeration IsNot Nothing Then CloseRecordsetEx(Impl_RecordsetEnumeration)
                        If Impl_StatusRecordsetEnumeration IsNot Nothing Then CloseRecordsetEx(Impl_StatusRecordsetEnumeration)
                        If Impl_ErrorRecordsetEnumeration IsNot Nothing Then CloseRecordsetEx(Impl_ErrorRecordsetEnumeration)
                        If Impl_DBConnection IsNot Nothing Then CloseDBConnectionEx(Impl_DBConnection)
                        Collect = False
                        Exit Function
                    End If
                    ' IsMDB tells ARKInfo which backend to write to. On Access no recordsets are
                    ' opened here, so the object gets only the database name passed to each
                    ' EnumerateObjectsEx call.
                    .IsMDB = False
                    .rsSQLConnct = Impl_RecordsetEnumeration
                    .rsStatus = Impl_StatusRecordsetEnumeration
                    .rsErrorInfo = Impl_ErrorRecordsetEnumeration
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    .IsMDB = True
                End If
            End With
            ' One enumeration call per pending server, using the credentials stored at the same
            ' index; DbName is passed even on the SQL backend.
            For iCount = 0 To UBound(StrServers)
                'call to enumerate the objects present on the machine
                With objARKInfo
                    .EnumerateObjectsEx(StrServers(iCount), N_Data_Handler.CollectionKey, N_Data_Handler.DbName(Me_Name), Arr_ServerUserAccounts(iCount), Arr_ServerPasswords(iCount))
                End With
            Next

            'clears all the objects created for DB & FS enumeration
            objARKInfo = Nothing

            ' Closing happens only on SQL, because only that branch opened recordsets and a
            ' connection.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(Impl_RecordsetEnumeration)
                CloseRecordsetEx(Impl_StatusRecordsetEnumeration)
                CloseRecordsetEx(Impl_ErrorRecordsetEnumeration)
                CloseDBConnectionEx(Impl_DBConnection)
            End If

            ' Only the first pending server's status is checked, against the database name from
            ' the filtering loop. The result of this call does not change the return value.
            If GetReportStatusWithTableName("\\" & StrServers(0), .CollectionKey, Prev_DBName, (N_Data_Handler.GStr_Interactive = "Y"), "EnumerationtblError", "EnumerationtblStatus", GStr_Status_Info) = True Then
                Exit Function
            End If

            Erase StrServers


        End With
    End Function

    ''' <summary>
    ''' Same flow as Collect, but each list entry carries its own server name, credentials and
    ''' domain name. The shares table is also updated with the domain after each enumeration, and
    ''' any exception yields False instead of propagating.
    ''' </summary>
    Public Function CollectFolderWithDictionary(ByRef varServers As List(Of DomainUserNameandPasswordInfo), ByVal ABForced As Boolean) As Boolean

        Dim sCount As Short
        Dim objARKInfo As Object
        Dim Impl_DBConnection As Object
        Dim Impl_RecordsetPermissions As Object
        Dim Impl_StatusRecordsetPermissions As Object
        Dim Impl_ErrorRecordsetPermissions As Object
        Dim GStr_Status_Info As String
        Dim Prev_DBName As String
        Dim Prev_CountQuery As String
        Dim StrServers() As String = Nothing
        Dim ItemCount As Int16
        Prev_CountQuery = String.Empty
        Prev_DBName = String.Empty
        Impl_DBConnection = Nothing
        Impl_RecordsetPermissions = Nothing
        Impl_StatusRecordsetPermissions = Nothing
        Impl_ErrorRecordsetPermissions = Nothing
        GStr_Status_Info = String.Empty
        Dim ServerName As String
        Try
            With N_Data_Handler

                CollectFolderWithDictionary = True
                ' -1 means no server is pending yet.
                ItemCount = -1


                ''For tblstatus table after forced scan
                ''if forced scan makes tblstatus of it servername empty
                If ABForced = True Then
                    ' Forced mode clears each listed server's rows and its status row for the
                    ' collection key, so the filter below treats it as pending.
                    For Each varServer As DomainUserNameandPasswordInfo In varServers
                        ServerName = String.Empty
                        ServerName = varServer.ServerName
                        For sCount = 0 To UBound(GStr_TableNames)
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                DeleteTableRows(GStr_TableNames(sCount), .DbName(Me_Name), "[ServerName]=" & DatabaseModule.Quotes("\\" & ServerName))
                            Else
                                DatabaseModule.ZapSQLTable(GStr_TableNames(sCount), .SingleSQLDbName(Me_Name), "[ServerName]=" & DatabaseModule.Quotes("\\" & ServerName))
                            End If
                        Next

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DeleteTableRows("tblStatus", .DbName(Me_Name), "Src=" & DatabaseModule.Quotes("\\" & ServerName) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                        Else
                            DatabaseModule.ZapSQLTable("[EnumerationtblStatus]", .SingleSQLDbName(Me_Name), "Src=" & DatabaseModule.Quotes("\\" & ServerName) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                        End If
                    Next
                End If
                ' Only names are collected here; credentials are read again from the list entries
                ' when enumerating.
                For Each varServer As DomainUserNameandPasswordInfo In varServers
                    ServerName = String.Empty
                    ServerName = varServer.ServerName
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Prev_CountQuery = "Select [ReportStatus] from tblstatus where [Src] = " & DatabaseModule.Quotes("\\" & ServerName) & " And [ReportName] = " & DatabaseModule.Quotes(.CollectionKey)
                        Prev_DBName = .DbName(Me_Name)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Prev_CountQuery = "Select [ReportStatus] from [Enumerationtblstatus] where [Src] = " & DatabaseModule.Quotes("\\" & ServerName) & " And [ReportName] = " & DatabaseModule.Quotes(.CollectionKey)
                        Prev_DBName = .SingleSQLDbName(Me_Name)
                    End If
                    If DatabaseModule.HasData(Prev_CountQuery, Prev_DBName) = False Then
                        ItemCount = ItemCount + 1
                        ReDim Preserve StrServers(ItemCount)
                        StrServers(ItemCount) = ServerName
                    End If

                Next

                ' With nothing pending, the function returns True before any COM object is
                ' created.
                If ItemCount = -1 Then
                    Exit Function
                End If

                ' variables for DB & FS enumeration
                objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
                With objARKInfo
                    .bstrInteractive = N_Data_Handler.GStr_Interactive
                    .ErrorLogFileName = N_Data_Handler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ' If any open fails, whatever was opened is closed and False is returned.
                        If GetSQLRecordSet(Impl_DBConnection, Impl_RecordsetPermissions, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from [EnumerationtblShares] where 1=2") = False _
                            OrElse GetSQLRecordSet(Impl_DBConnection, Impl_StatusRecordsetPermissions, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from [EnumerationtblStatus] where 1=2") = False _
                            OrElse GetSQLRecordSet(Impl_DBConnection, Impl_ErrorRecordsetPermissions, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from  [EnumerationtblError] where 1=2") = False Then
                            CloseRecordsetEx(Impl_RecordsetPermissions)
                            CloseRecordsetEx(Impl_StatusRecordsetPermissions)
                            CloseRecordsetEx(Impl_ErrorRecordsetPermissions)
                            CloseDBConnectionEx(Impl_DBConnection)
                            CollectFolderWithDictionary = False
                            Exit Function
                        End If
                        .IsMDB = False
                        .rsSQLConnct = Impl_RecordsetPermissions
                        .rsStatus = Impl_StatusRecordsetPermissions
                        .rsErrorInfo = Impl_ErrorRecordsetPermissions
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        .IsMDB = True
                    End If
                End With
                ' The list is walked again and entries whose name is not pending are skipped.
                ' Array.IndexOf compares strings exactly and case-sensitively, and a name listed
                ' twice is enumerated for each entry.
                For Each varServer As DomainUserNameandPasswordInfo In varServers
                    If Array.IndexOf(StrServers, varServer.ServerName) < 0 Then Continue For

                    ServerName = varServer.ServerName
                    'call to enumerate the objects present on the machine
                    With objARKInfo
                        ' Credentials come from the list entry itself, not from a parallel array.
                        .EnumerateObjectsEx(ServerName, N_Data_Handler.CollectionKey, N_Data_Handler.DbName(Me_Name), varServer.UserName, varServer.Password)
                    End With
                    ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                    ' whichever backend is active. The entry's domain name is applied to that
                    ' server's share rows.
                    DatabaseModule.UpdateSharesWithDomainInfo(ServerName, .CollectionKey, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName(Me_Name), .SingleSQLDbName(Me_Name)), varServer.DomainName, "Enumeration")

                Next

                'clears all the objects created for DB & FS enumeration
                objARKInfo = Nothing

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    CloseRecordsetEx(Impl_RecordsetPermissions)
                    CloseRecordsetEx(Impl_StatusRecordsetPermissions)
                    CloseRecordsetEx(Impl_ErrorRecordsetPermissions)
                    CloseDBConnectionEx(Impl_DBConnection)
                End If

                ' As in Collect, only StrServers(0) is checked, and the result does not alter the
                ' return value.
                If GetReportStatusWithTableName("\\" & StrServers(0), .CollectionKey, Prev_DBName, (N_Data_Handler.GStr_Interactive = "Y"), "EnumerationtblError", "EnumerationtblStatus", GStr_Status_Info) = True Then
                    Exit Function
                End If

                Erase StrServers


            End With
        Catch ex As Exception
            ' Exceptions are logged and not rethrown. The caller receives False.
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "CollectFolderWithDictionary")
            CollectFolderWithDictionary = False
        End Try
    End Function


    ''' <summary>
    ''' Collects domain accounts for one server, keyed in tblStatus by MSysDCAccountsTables. No path
    ''' sets the result to False, and exceptions reach the caller because there is no Try block.
    ''' </summary>
    Public Function CollectUsersAndGroups(ByRef strServerName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal ABForced As Boolean) As Boolean

        Dim Collection_DCObjects As ADObjectEnumeration
        Dim DB_Name As String = String.Empty
        Dim Prev_CountQuery As String = String.Empty
        Dim GStr_Status_Info As String = String.Empty
        With N_Data_Handler
            CollectUsersAndGroups = True

            ' Forced mode deletes the server's account rows and its status row so the HasData
            ' check lets collection run again.
            If ABForced = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DeleteTableRows("tblDcAllAccounts", .DbName(Me_Name), "[ServerName]=" & DatabaseModule.Quotes("\\" & strServerName))
                    DeleteTableRows("tblStatus", .DbName(Me_Name), "Src=" & DatabaseModule.Quotes("\\" & strServerName) & " And ReportName=" & DatabaseModule.Quotes(MSysDCAccountsTables))
                Else
                    DatabaseModule.ZapSQLTable("[EnumerationtblDcAllAccounts]", .SingleSQLDbName(Me_Name), "[ServerName]=" & DatabaseModule.Quotes("\\" & strServerName))
                    DatabaseModule.ZapSQLTable("[EnumerationtblStatus]", .SingleSQLDbName(Me_Name), "Src=" & DatabaseModule.Quotes("\\" & strServerName) & " And ReportName=" & DatabaseModule.Quotes(MSysDCAccountsTables))
                End If
            End If

            ' DB_Name is chosen in the same step as the query, and the status check at the end
            ' reuses it.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Prev_CountQuery = "Select [ReportStatus] from tblstatus where [Src] = " & DatabaseModule.Quotes("\\" & strServerName) & " And [ReportName] = " & DatabaseModule.Quotes(MSysDCAccountsTables)
                DB_Name = .DbName(Me_Name)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Prev_CountQuery = "Select [ReportStatus] from [Enumerationtblstatus] where [Src] = " & DatabaseModule.Quotes("\\" & strServerName) & " And [ReportName] = " & DatabaseModule.Quotes(MSysDCAccountsTables)
                DB_Name = .SingleSQLDbName(Me_Name)
            End If

            ' Collection runs only when the server has no status row for the DC account report.
            If DatabaseModule.HasData(Prev_CountQuery, DB_Name) = False Then
                ' A new ADObjectEnumeration is configured from the data handler and this object's
                ' properties, used for a single CollectObjects call, and then released.
                Collection_DCObjects = New ADObjectEnumeration
                Collection_DCObjects.IsInteractive = N_Data_Handler.GStr_Interactive
                Collection_DCObjects.ErrorLogFileName = N_Data_Handler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                Collection_DCObjects.AppPath = N_Data_Handler.GStr_Path
                Collection_DCObjects.ConnectionMGRObject = l_ConnectionMGRObject
                ' The window handle set through PermissionsReportFolderNameWindowHandle is passed
                ' on as the main window handle.
                Collection_DCObjects.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                Collection_DCObjects.CollectObjects(strServerName, strDomainName, strUserName, strPassword)
                Collection_DCObjects = Nothing
            End If


            ' The status is read for this server under MSysDCAccountsTables; either outcome leaves
            ' the return value True.
            If GetReportStatusWithTableName("\\" & strServerName, MSysDCAccountsTables, DB_Name, (N_Data_Handler.GStr_Interactive = "Y"), "EnumerationtblError", "EnumerationtblStatus", GStr_Status_Info) = True Then
                Exit Function
            End If
        End With
    End Function
End Class
